using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace IXRARIX.Core.Units
{
    /// <summary>
    /// The units system. Values are held internally in one base unit per quantity: inches,
    /// kips, ksi (kip/in², also for pressures), kip-in, radians and their products. Each quantity is
    /// shown in the display unit that the current unit style chooses for it, and typed values are
    /// converted back to the base unit.
    /// </summary>
    public static class Unit
    {
        #region Unit tables

        private const string cImperial = "Imperial";
        private const string cMetric = "Metric";

        // Base-unit conversions: millimetres per inch and kilonewtons per kip.
        private const double cMm = 25.4;
        private const double cKN = 4.4482216152605;
        private const double cMPa = cKN * 1000.0 / (cMm * cMm);

        /// <summary>
        /// One display unit: its label, how many of it make one base unit, and the decimals shown
        /// by default.
        /// </summary>
        private sealed class UnitOption
        {
            public readonly string Name;
            public readonly double Factor;
            public readonly int Decimals;

            public UnitOption(string name, double factor, int decimals)
            {
                Name = name;
                Factor = factor;
                Decimals = decimals;
            }
        }

        private static UnitOption[] Options(params object[] nameFactorDecimals)
        {
            var options = new UnitOption[nameFactorDecimals.Length / 3];
            for (int i = 0; i < options.Length; i++)
                options[i] = new UnitOption((string)nameFactorDecimals[3 * i], Convert.ToDouble(nameFactorDecimals[3 * i + 1]), (int)nameFactorDecimals[3 * i + 2]);
            return options;
        }

        /// <summary>
        /// The display units offered for each quantity. The first is the Imperial style's choice,
        /// the second the Metric style's; a quantity with one unit uses it in both.
        /// </summary>
        private static readonly Dictionary<ETUnit, UnitOption[]> sOptions = new Dictionary<ETUnit, UnitOption[]>
        {
            { ETUnit.UNITLESS_UNIT, Options("", 1.0, 5) },
            { ETUnit.LENGTH_SMALL_UNIT, Options("in", 1.0, 3, "mm", cMm, 1, "cm", cMm / 10, 2, "m", cMm / 1000, 4, "ft", 1 / 12.0, 3) },
            { ETUnit.LENGTH_LARGE_UNIT, Options("ft", 1 / 12.0, 3, "m", cMm / 1000, 3, "in", 1.0, 2, "mm", cMm, 0) },
            { ETUnit.AREA_SMALL_UNIT, Options("in²", 1.0, 3, "mm²", cMm * cMm, 0, "cm²", cMm * cMm / 100, 2) },
            { ETUnit.SECTION_MODULUS_UNIT, Options("in³", 1.0, 3, "mm³", Math.Pow(cMm, 3), 0, "cm³", Math.Pow(cMm, 3) / 1e3, 1) },
            { ETUnit.INERTIA_UNIT, Options("in⁴", 1.0, 2, "mm⁴", Math.Pow(cMm, 4), 0, "cm⁴", Math.Pow(cMm, 4) / 1e4, 1) },
            { ETUnit.WARPING_CONSTANT_UNIT, Options("in⁶", 1.0, 1, "mm⁶", Math.Pow(cMm, 6), 0, "cm⁶", Math.Pow(cMm, 6) / 1e6, 0) },
            { ETUnit.FORCE_UNIT, Options("kip", 1.0, 2, "kN", cKN, 2, "lb", 1000.0, 0, "N", cKN * 1000, 0) },
            { ETUnit.MOMENT_UNIT, Options("kip-ft", 1 / 12.0, 2, "kN-m", cKN * cMm / 1000, 2, "kip-in", 1.0, 1, "N-mm", cKN * 1000 * cMm, 0) },
            { ETUnit.STRESS_UNIT, Options("ksi", 1.0, 3, "MPa", cMPa, 2, "psi", 1000.0, 0, "kPa", cMPa * 1000, 0) },
            { ETUnit.PRESSURE_UNIT, Options("psf", 144000.0, 1, "kPa", cMPa * 1000, 2, "ksf", 144.0, 3, "psi", 1000.0, 2) },
            { ETUnit.ANGLE_UNIT, Options("deg", 180 / Math.PI, 2) },
            { ETUnit.CURVATURE_UNIT, Options("1/in", 1.0, 7, "1/mm", 1 / cMm, 9, "1/m", 1000 / cMm, 6) },
            { ETUnit.BENDING_STIFFNESS_UNIT, Options("kip-in²", 1.0, 0, "kN-m²", cKN * cMm * cMm / 1e6, 1, "kip-ft²", 1 / 144.0, 1) },
        };

        private static readonly string[] sStyleNames = { cImperial, cMetric };

        private static readonly Dictionary<ETUnit, UnitOption> sCurrent = new Dictionary<ETUnit, UnitOption>();

        private static string sUnitStyle;

        static Unit()
        {
            UnitStyle = cImperial;
        }

        #endregion

        #region Unit style

        /// <summary>
        /// Chooses the starting unit style from the machine's region: Metric where the region
        /// measures in metric, Imperial otherwise.
        /// </summary>
        public static bool InitializeUnitsStystem()
        {
            UnitStyle = RegionInfo.CurrentRegion.IsMetric ? cMetric : cImperial;
            return true;
        }

        public static IEnumerable<string> UnitStyleNames => sStyleNames;

        /// <summary>
        /// The current unit style; setting it changes the display unit of every quantity.
        /// </summary>
        public static string UnitStyle
        {
            get { return sUnitStyle; }
            set
            {
                int index = Array.IndexOf(sStyleNames, value);
                if (index < 0)
                    throw new ArgumentException("Unknown unit style: " + value);
                lock (sCurrent)
                {
                    foreach (var pair in sOptions)
                        sCurrent[pair.Key] = pair.Value[Math.Min(index, pair.Value.Length - 1)];
                    sUnitStyle = value;
                }
            }
        }

        #endregion

        #region Conversion

        private static UnitOption Current(ETUnit unit)
        {
            lock (sCurrent)
                return sCurrent[unit];
        }

        private static UnitOption Find(ETUnit unit, string name) =>
            sOptions[unit].FirstOrDefault(o => string.Equals(o.Name, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>
        /// Display units per base unit for the current display unit: display value = factor * internal value.
        /// </summary>
        public static double unitFactor(ETUnit unit) => Current(unit).Factor;

        /// <summary>
        /// Display units per base unit for the named unit; throws for a name the quantity does not offer.
        /// </summary>
        public static double unitFactor(ETUnit unit, string unitName)
        {
            var option = Find(unit, unitName);
            if (option == null)
                throw new ArgumentException("Unknown unit " + unitName + " for " + unit);
            return option.Factor;
        }

        /// <summary>
        /// The names of the display units offered for the quantity.
        /// </summary>
        public static IEnumerable<string> unitOptionNames(ETUnit unit) => sOptions[unit].Select(o => o.Name);

        /// <summary>
        /// The quantities that have display units.
        /// </summary>
        public static IEnumerable<ETUnit> Quantities => sOptions.Keys;

        /// <summary>
        /// The display unit the named unit style chooses for the quantity.
        /// </summary>
        public static string styleUnitName(ETUnit unit, string style)
        {
            var options = sOptions[unit];
            return options[Math.Min(Math.Max(Array.IndexOf(sStyleNames, style), 0), options.Length - 1)].Name;
        }

        /// <summary>
        /// Makes the named unit the quantity's display unit, until the unit style is set again.
        /// </summary>
        public static void SetDisplayUnit(ETUnit unit, string unitName)
        {
            var option = Find(unit, unitName);
            if (option == null)
                throw new ArgumentException("Unknown unit " + unitName + " for " + unit);
            lock (sCurrent)
                sCurrent[unit] = option;
        }

        #endregion

        #region Formatting

        /// <summary>
        /// The label of the current display unit, empty for unitless values.
        /// </summary>
        public static string showUnit(ETUnit unit) => Current(unit).Name;

        /// <summary>
        /// Writes an internal value in the current display unit. digits is the number of decimals
        /// (the display unit's default, plus DisplayPrecision.ExtraDecimals, when negative); NICE_UNIT drops trailing zeros.
        /// </summary>
        public static string show(ETUnit unit, double value, ETUnitFormat format, int digits, ETShowUnit showUnit)
        {
            var option = Current(unit);
            double v = value * option.Factor;
            string text;

            if (double.IsNaN(v) || double.IsInfinity(v))
                text = v.ToString(CultureInfo.CurrentCulture);
            else if (format == ETUnitFormat.SCIENTIFIC_NOTATION)
                text = v.ToString("0." + new string('#', digits < 0 ? 3 : digits) + "E+0", CultureInfo.CurrentCulture);
            else
            {
                int decimals = digits < 0 ? option.Decimals + Support.DisplayPrecision.ExtraDecimals : digits;
                // A value that rounds to zero is written without a minus sign.
                if (Math.Round(v, Math.Min(decimals, 15)) == 0.0)
                    v = 0.0;
                char digit = format == ETUnitFormat.FIXED_UNIT ? '0' : '#';
                text = v.ToString(decimals > 0 ? "#,##0." + new string(digit, decimals) : "#,##0", CultureInfo.CurrentCulture);
            }

            if (showUnit == ETShowUnit.SHOW_UNIT && option.Name.Length > 0)
                text += " " + option.Name;
            return text;
        }

        public static string ShowWithUnit(double value, ETUnit unit) =>
            show(unit, value, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT);

        #endregion

        #region Parsing

        private static readonly Regex sValueAndUnit = new Regex(@"^\s*([-+]?[0-9.,]*[0-9](?:[eE][-+]?[0-9]+)?)\s*(.*?)\s*$");

        /// <summary>
        /// Reads a typed value, with an optional unit label after the number (the current display
        /// unit when none), and returns it in the base unit. On an error 0 is returned. A specified
        /// range runs from minimum to maximum, in base units.
        /// </summary>
        public static double parse(ETUnit unit, string text, out ETUnitError error, ETUnitRange range,
                                   double minimum = double.NegativeInfinity, double maximum = double.PositiveInfinity)
        {
            var match = sValueAndUnit.Match(text ?? "");
            if (!match.Success || !double.TryParse(match.Groups[1].Value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out double v))
            {
                error = ETUnitError.NOT_A_NUMBER_ERROR;
                return 0;
            }

            var option = match.Groups[2].Value.Length == 0 ? Current(unit) : Find(unit, match.Groups[2].Value);
            if (option == null)
            {
                error = ETUnitError.UNKNOWN_UNIT_ERROR;
                return 0;
            }

            double value = v / option.Factor;
            bool inRange = InRange(value, range, minimum, maximum);
            error = inRange ? ETUnitError.NO_UNIT_ERROR : ETUnitError.OUT_OF_RANGE_ERROR;
            return inRange ? value : 0;
        }

        /// <summary>
        /// Whether a value in base units lies in the range; a specified range runs from minimum to
        /// maximum.
        /// </summary>
        public static bool InRange(double value, ETUnitRange range, double minimum, double maximum)
        {
            return range == ETUnitRange.POSITIVE_VALUE ? value > 0
                 : range == ETUnitRange.NOT_NEGATIVE_VALUE ? value >= 0
                 : range == ETUnitRange.NOT_ZERO_VALUE ? value != 0
                 : range == ETUnitRange.SPECIFIED_RANGE ? value >= minimum && value <= maximum
                 : true;
        }

        #endregion
    }
}
