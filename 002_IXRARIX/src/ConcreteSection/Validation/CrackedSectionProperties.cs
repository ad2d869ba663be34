/*
 * Checks a four-token result command. Token 1 names a result case, token 2 picks a cracked
 * property (x or y), and token 3 is a cracking curvature. The first failing step returns its
 * message; otherwise the parsed curvature and the property value go to ValidateValue.
 */
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Utility;
using IXRARIX.WPF.Core.Commands.Actions.ActionValidation;
using System.Collections.Generic;

namespace IXRARIX.ConcreteSection.Validation
{
    internal class CrackedSectionProperties : BaseResultAction
    {
        protected override string Validate(IReadOnlyList<string> tokens)
        {
            string validationError = CheckNumberOfTokens(tokens, 4);
            // A null or empty message from the count check means exactly four tokens were given.
            if (string.IsNullOrEmpty(validationError) is not true) { return validationError; }
            ResultCase outputCase = GetResultCase(tokens[1]);
            if (outputCase is null) { return Fail($"Cannot find output case '{tokens[1]}' in section file"); }
            double? moment = GetMoment(tokens[2], outputCase);
            if (moment is null) { return Fail($"Cannot find property '{tokens[2]}' in output case"); }
            double? crackCurvature = DoubleUtility.TryParse(tokens[3]);
            if (crackCurvature is null) { return Fail($"Cannot parse '{tokens[3]}' as a cracking curvature"); }
            return ValidateValue(crackCurvature.Value, moment.Value);
        }

        /// <summary>
        /// Lower-casing makes "CrackMomentX" match. A null or unknown name gives null, which
        /// Validate reports as a missing property.
        /// </summary>
        private static double? GetMoment(string str, ResultCase outputCase) => str?.ToLower() switch
        {
            "crackmomentx" => outputCase.Icrx,
            "crackmomenty" => outputCase.Icry,
            _ => null
        };
    }
}
