/*
 * Validation command that compares one initial-stiffness result of the open project with an
 * expected number. It needs three tokens: tokens[1] picks the result by key and tokens[2] is the
 * expected value. Each failed check returns a Fail message; otherwise ValidateValue makes the
 * comparison.
 */
using System;
using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Analysis;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Validation
{
    class InitialStiffnessProperties : BaseResultAction
    {
        public InitialStiffnessProperties()
            : base("InitialStiffnessProperties")
        {
        }

        protected override string Validate(IReadOnlyList<string> tokens)
        {
            string numTokensCheck = CheckNumberOfTokens(tokens, 3);
            if (!string.IsNullOrEmpty(numTokensCheck))
            {
                return numTokensCheck;
            }

            // This is checked before the key is parsed, so missing results fail even when the key
            // is also bad.
            InitialStiffness results = Controller.Project.InitialStiffness;
            if (results is null)
            {
                return Fail("Initial stiffness not available.");
            }

            // Parse the desired value from the results.
            double? resultValue = ParseResultValue(tokens[1], results);
            if (!resultValue.HasValue)
            {
                return Fail($"Unable to get '{tokens[1]}'.");
            }

            // Parse the expected value.
            double? expectedValue = DoubleUtility.TryParse(tokens[2]);
            if (!expectedValue.HasValue)
            {
                return Fail($"Unable to parse the expected value ({tokens[2]}).");
            }

            // Perform the validation of the given values.
            return ValidateValue(expectedValue.Value, resultValue.Value);
        }

        /// <summary>
        /// Matching ignores case, so "EI" and "ei" both return E_Initial. A null or unknown key
        /// returns null, which Validate reports as "Unable to get".
        /// </summary>
        private static double? ParseResultValue(string sKey, InitialStiffness props)
        {
            switch (sKey?.ToLower())
            {
                case "ei":
                    return props.E_Initial;
                case "ixt":
                    return props.Ix_TopComp;
                case "ixb":
                    return props.Ix_BottomComp;
                case "iyr":
                    return props.Iy_RightComp;
                case "iyl":
                    return props.Iy_LeftComp;
            }

            return null;
        }
    }
}
