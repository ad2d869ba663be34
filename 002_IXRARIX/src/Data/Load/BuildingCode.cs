/*
 * Reads each load combination line into terms of alternatives, each alternative a signed factor
 * and an ASCE 7 symbol, and later expands them over a project's service cases. AddCombination
 * rejects unknown symbols or factors with an IXRARIXException. Generate filters the loaded cases,
 * turns each alternative into options through Options and SeismicFactor, multiplies the terms'
 * options out, and makes one combination through the caller's factory for each product,
 * overstrength pass and live load reduction.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Load
{
    /// <summary>
    /// One building code's load combinations, kept as written in the code (see BuildingCodes.txt)
    /// and expanded over a project's service cases.
    /// </summary>
    public class BuildingCode
    {
        /// <summary>
        /// The whole text must be digits and dots followed by letters: "1.6Lr" gives "1.6" and
        /// "Lr", and "Lr" gives an empty factor. A sign or space fails here; "1.2.3D" matches but
        /// fails in ParseFactor.
        /// </summary>
        private static readonly Regex sTerm = new Regex(@"^([0-9.]*)([A-Za-z]+)$");

        private readonly string mName;
        private readonly string mShortName;
        private readonly CombinationType mCombinationType;
        /// <summary>
        /// Per combination, its terms; per term, its alternatives as factor and symbol.
        /// </summary>
        private readonly List<List<List<(double Factor, string Symbol)>>> mCombinations;

        public BuildingCode(string name, string shortName, CombinationType type)
        {
            mName = name;
            mShortName = shortName;
            mCombinationType = type;
            mCombinations = new List<List<List<(double Factor, string Symbol)>>>();
        }

        public string Name => mName;
        public CombinationType CombinationType => mCombinationType;

        /// <summary>
        /// Reads "1.2D + 1.6(Lr|S|R) + (1.0L|0.5W)" or "0.9D + 1.0E - 1.0Ev". A factor before the
        /// parentheses multiplies each alternative; a missing factor is 1.
        /// </summary>
        public void AddCombination(string equation)
        {
            var terms = new List<List<(double Factor, string Symbol)>>();
            // Turning " - " into " + -" lets one split on " + " keep each sign with its term:
            // "0.9D + 1.0E - 1.0Ev" gives "0.9D", "1.0E" and "-1.0Ev". "D+L" without spaces stays
            // one term and fails the regex.
            foreach (string text in equation.Replace(" - ", " + -").Split(" + "))
            {
                string term = text.Trim();
                double sign = term.StartsWith("-") ? -1.0 : 1.0;
                term = term.TrimStart('-');
                int open = term.IndexOf('(');
                // Only text before a '(' past index 0 is an outer factor: "1.6(Lr|S|R)" gives 1.6
                // with inner "Lr|S|R", while "(1.0L|0.5W)" keeps 1.
                double outer = open > 0 ? ParseFactor(term.Substring(0, open), equation) : 1.0;
                string inner = open >= 0 ? term.Substring(open + 1).TrimEnd(')') : term;
                terms.Add(inner.Split('|').Select(a => ParseAlternative(a.Trim(), sign * outer, equation)).ToList());
            }
            mCombinations.Add(terms);
        }

        private static (double, string) ParseAlternative(string text, double multiplier, string equation)
        {
            Match match = sTerm.Match(text);
            // BuildingCodes.LoadDatabase catches this exception and reports the line.
            if (!match.Success || Sources(match.Groups[2].Value) == null)
            {
                throw new IXRARIXException("Unknown load term '" + text + "' in '" + equation + "'.");
            }
            double factor = match.Groups[1].Length == 0 ? 1.0 : ParseFactor(match.Groups[1].Value, equation);
            return (multiplier * factor, match.Groups[2].Value);
        }

        private static double ParseFactor(string text, string equation)
        {
            if (!double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double factor))
            {
                throw new IXRARIXException("Unknown load factor '" + text + "' in '" + equation + "'.");
            }
            return factor;
        }

        /// <summary>
        /// The load sources a symbol stands for; Ev acts on the dead load.
        /// </summary>
        private static LoadSource[] Sources(string symbol)
        {
            switch (symbol)
            {
                case "D":
                case "Ev": return new[] { LoadSource.Dead_Loads };
                case "L": return new[] { LoadSource.Live_Loads };
                case "Lr": return new[] { LoadSource.Roof_Live_Loads };
                case "S": return new[] { LoadSource.Snow_Loads };
                case "R": return new[] { LoadSource.Rain_Loads };
                case "W": return new[] { LoadSource.Wind_X_Loads, LoadSource.Wind_Y_Loads };
                case "E": return new[] { LoadSource.Seismic_X_Loads, LoadSource.Seismic_Y_Loads };
                default: return null;
            }
        }

        /// <summary>
        /// Expands every combination over the loaded cases that take part in building codes.
        /// Combinations holding E come twice, with rho and with Omega0. Each live load reduction
        /// factor adds a copy of the combinations holding live load, with the live factor scaled.
        /// </summary>
        public List<BaseFactoredCombination<T>> Generate<T>(IEnumerable<T> serviceCases, ICodeCombinationCriteria criteria, CombinationType type,
            Func<BaseFactoredCombination<T>> factory, bool includeInAnalysis, IReadOnlyList<double> liveLoadReductions) where T : class, IServiceCase, IID
        {
            // The filtered list is made once and shared by every combination.
            List<T> loaded = serviceCases.Where(sc => sc.IncludeInBuildingCodes && sc.LoadCount > 0).ToList();
            var result = new List<BaseFactoredCombination<T>>();
            for (int n = 0; n < mCombinations.Count; n++)
            {
                var terms = mCombinations[n];
                bool seismic = terms.Any(term => term.Any(a => a.Symbol == "E"));
                // Only E, not Ev, makes a combination seismic; false uses rho and true uses Omega0
                // in SeismicFactor.
                foreach (bool overstrength in seismic ? new[] { false, true } : new[] { false })
                {
                    var options = terms.Select(term => term.SelectMany(a => Options(a.Factor, a.Symbol, loaded, criteria, overstrength)).ToList()).ToList();
                    // A combination whose second term (or only term) has no option is skipped:
                    // "1.2D + 1.6(Lr|S|R) + ..." gives nothing without Lr, S or R cases, while
                    // other empty terms just drop out below.
                    if (options[terms.Count > 1 ? 1 : 0].Count == 0)
                    {
                        continue;
                    }

                    // Starting from one empty product, each non-empty term multiplies in its
                    // options: one dead option, two for Lr and S, and five for one L option plus a
                    // Wind X and a Wind Y case with both signs give 1 × 2 × 5 = 10 products.
                    IEnumerable<List<List<(T Case, double Factor)>>> products = new[] { new List<List<(T, double)>>() };
                    foreach (var termOptions in options.Where(o => o.Count > 0))
                    {
                        products = products.SelectMany(p => termOptions.Select(o => new List<List<(T, double)>>(p) { o }));
                    }

                    foreach (var product in products)
                    {
                        bool hasLive = product.Any(o => o.Any(p => p.Case.LoadSource == LoadSource.Live_Loads));
                        // A product holding live load is made unreduced, then once per reduction:
                        // reductions [0.8] turn a 1.6 live factor into 1.6 and 1.28.
                        // Roof_Live_Loads is not scaled.
                        foreach (double reduction in hasLive ? new[] { 1.0 }.Concat(liveLoadReductions) : new[] { 1.0 })
                        {
                            BaseFactoredCombination<T> combo = factory();
                            // The 1-based place of the combination in the file, so all its copies
                            // share one name.
                            combo.Name = mShortName + " " + (n + 1);
                            combo.CodeName = mName;
                            combo.CombinationType = type;
                            combo.IsAutoGenerated = true;
                            combo.IncludeInAnalysis = includeInAnalysis;
                            combo.IsSeismicOS = overstrength;
                            foreach (var (serviceCase, factor) in product.SelectMany(o => o))
                            {
                                combo.AddServiceCase(serviceCase, serviceCase.LoadSource == LoadSource.Live_Loads ? factor * reduction : factor);
                            }
                            result.Add(combo);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// The ways one alternative can enter a combination: all cases of a source together, or
        /// each wind or seismic case alone with either sign.
        /// </summary>
        private static IEnumerable<List<(T Case, double Factor)>> Options<T>(double factor, string symbol, List<T> loaded,
            ICodeCombinationCriteria criteria, bool overstrength) where T : class, IServiceCase, IID
        {
            LoadSource[] sources = Sources(symbol);
            List<T> cases = loaded.Where(sc => sources.Contains(sc.LoadSource)).ToList();
            if (symbol == "Ev")
            {
                // "-1.0Ev" with SDS 0.5 puts every dead case in at -0.1.
                factor *= 0.2 * criteria.SDS;
            }
            // The first source is enough: W and E each name two directional sources, every other
            // symbol one non-directional source.
            if (!LoadUtilities.IsDirectionalSource(sources[0]))
            {
                // Non-directional cases enter together as one option, or give none when no case is
                // loaded.
                return cases.Count == 0 ? Enumerable.Empty<List<(T, double)>>() : new[] { cases.Select(sc => (sc, factor)).ToList() };
            }
            return cases.SelectMany(sc =>
            {
                // 1.0E with RhoX 1.3 gives each Seismic X case alone at +1.3 and at -1.3.
                double f = factor * SeismicFactor(sc.LoadSource, criteria, overstrength);
                return new[] { new List<(T, double)> { (sc, f) }, new List<(T, double)> { (sc, -f) } };
            });
        }

        /// <summary>
        /// rho (ASCE 7 12.3.4) or Omega0 (12.4.3) of the seismic case's direction; 1 for wind.
        /// </summary>
        private static double SeismicFactor(LoadSource source, ICodeCombinationCriteria criteria, bool overstrength)
        {
            switch (source)
            {
                case LoadSource.Seismic_X_Loads: return overstrength ? criteria.OmegaX : criteria.RhoX;
                case LoadSource.Seismic_Y_Loads: return overstrength ? criteria.OmegaY : criteria.RhoY;
                default: return 1.0;
            }
        }
    }
}
