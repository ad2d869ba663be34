/*
 * Turns StrengthReduction values into short names and a user-facing sentence about applied
 * factors, and exposes a list of the enum's values built when the class is first used.
 * StrengthReductionDisplay reuses Name for the ACI and CSA cases. Both methods throw
 * IXRARIXException for any value outside the three handled cases.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data.Analysis;

namespace IXRARIX.ConcreteSection.Data
{
    public static class CriteriaHelpers
    {
        private static readonly Lazy<IReadOnlyList<StrengthReduction>> lazyStrengthReductions;
        /// <summary>
        /// Assigned in the static constructor, so it holds its values before any member of the
        /// class is used.
        /// </summary>
        public static readonly IReadOnlyList<StrengthReduction> StrengthReductions;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string Name(this StrengthReduction strengthReduction)
        {
            switch (strengthReduction)
            {
                case StrengthReduction.None:
                    return "None";
                case StrengthReduction.ACI:
                    return "ACI";
                case StrengthReduction.CSA:
                    return "CSA";
                default:
                    throw new IXRARIXException("Unknown type.");
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string StrengthReductionDisplay(StrengthReduction design, ConfinmentReinfType reinf)
        {
            switch (design)
            {
                case StrengthReduction.None:
                    // The confinement reinforcement argument is ignored when no factors were
                    // applied.
                    return "Strength reduction factors were not applied";
                case StrengthReduction.ACI:
                case StrengthReduction.CSA:
                    return "Strength reduction factors were applied for '" + design.Name() + "' with '" + reinf.Description() + "'";
                default:
                    throw new IXRARIXException("Unknown type.");
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static CriteriaHelpers()
        {
            lazyStrengthReductions = EnumHelpers.BuildLazyCollection<StrengthReduction>();
            // Reading Value here builds the lazy list at once rather than on its first access.
            StrengthReductions = lazyStrengthReductions.Value;
        }
    }
}
