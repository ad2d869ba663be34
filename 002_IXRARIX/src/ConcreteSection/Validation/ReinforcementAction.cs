/*
 * Validation command that checks one result value of a named reinforcement bar in a named result
 * case. It needs five tokens: the bar name, the result case, the result key and the expected
 * value, at indices 1 to 4. The lookups run in that order and stop at the first failure with a
 * Fail message naming what was missing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Utility;
using Reinforcement = IXRARIX.ConcreteSection.Data.Structure.Reinforcement;

namespace IXRARIX.ConcreteSection.Validation
{
    /// <summary>
    /// Gets the Validation results for a given Reinforcement.
    /// </summary>
    public class ReinforcementAction : BaseResultAction
    {
        public ReinforcementAction()
            : base("Reinforcement")
        {
        }

        protected override string Validate(IReadOnlyList<string> tokens)
        {
            string numTokensCheck = CheckNumberOfTokens(tokens, 5);
            if (!string.IsNullOrEmpty(numTokensCheck))
            {
                return numTokensCheck;
            }

            Reinforcement reinforcement = ObjectByName<Reinforcement>(tokens[1]);
            if (reinforcement is null)
            {
                return Fail($"Reinforcement '{tokens[1]}' does not exist in project.");
            }

            ResultCase resultCase = GetResultCase(tokens[2]);
            if (resultCase is null)
            {
                return Fail($"Result case for '{reinforcement.Name}' in '{tokens[2]}' is missing.");
            }

            // A null here means GetResult found no result for this bar in the case, even though
            // the case itself exists.
            ReinforcementResult result = GetResult(resultCase, reinforcement);
            if (result is null)
            {
                return Fail($"Cannot match Reinforcement '{reinforcement.Name}' to the result case {resultCase.FullName}.");
            }
            
            // Parse the desired value from the results.
            double? resultValue = ParseResultValue(tokens[3], result);
            if (!resultValue.HasValue)
            {
                return Fail($"Unable to get '{tokens[3]}' from the desired result case.");
            }

            // Parse the expected value.
            double? expectedValue = DoubleUtility.TryParse(tokens[4]);
            if (!expectedValue.HasValue)
            {
                return Fail($"Unable to parse the expected value ({tokens[4]}).");
            }

            // Perform the validation of the given values.
            return ValidateValue(expectedValue.Value, resultValue.Value);
        }

        /// <summary>
        /// Only "fz" (in any letter case) is recognised, and it returns AxialForce. Every other
        /// key, including null, returns null.
        /// </summary>
        private static double? ParseResultValue(string sKey, ReinforcementResult result)
        {
            switch (sKey?.ToLower())
            {
                case "fz":
                    return result.AxialForce;

                default:
                    return null;
            }
        }
    }
}
